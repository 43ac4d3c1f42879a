' INI_ members run 0 to 19 explicitly; the caller-named members continue implicitly from [Global]
' = 20 to rdZVEXTINI = 39.
Namespace common.contracts
Public Enum IniDateien As Integer
    INI_SETPREP = 0
    INI_BENUTZER = 1
    INI_RAFAX = 2
    INI_32EMAIL = 3
    INI_32STISCH = 4
    INI_GLOBAL = 5
    INI_RECHTE = 6
    INI_32TEXT = 7
    INI_32DRUCK = 8
    INI_32DRFRMT = 9
    INI_32PA = 10
    INI_32TELENO = 11
    INI_32SMS = 12
    INI_RAWORD = 13
    INI_DISKMB = 14
    INI_ZVEXT = 15
    INI_RAGEB = 16
    INI_ADRESS = 17
    INI_AKTE = 18
    INI_32GEB = 19
    ' Named by callers in other parts.
    [Global]
    ''' <summary>
    ''' The rd names are not aliases of the INI_ names: rdAKTEINI is 24 while INI_AKTE is 18, so
    ''' comparing one with the other fails.
    ''' </summary>
    rd32GebINI
    rd32StammINI
    rdADRESSINI
    rdAKTEINI
    rdDISKMBINI
    rdGLOBALALGEMEININI
    rdGLOBALINI
    rdGLOBALINI_PA
    rdGLOBALINIDRFRMT
    rdGLOBALSMS
    rdGLOBALTELENOINI
    rdMAILINI
    rdRAFAXINI
    rdRAGEBINI
    rdRAUSERINI
    rdRAWORDINI
    rdRECHTEINI
    rdTEXTINI
    rdZVEXTINI
End Enum
End Namespace
