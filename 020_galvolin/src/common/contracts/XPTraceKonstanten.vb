' Defines two Long flag enums for tracing. XPtraceSysDebug gives each name a single power of two
' from bit 0 to bit 62, besides the special values -1 and 0, while XPtraceAssemblyDebug gives bits
' 0 to 25 to modules and then counts on with consecutive values. Values above bit 30 need the Long
' type, so masks built from them with Or and tested with And have to stay Long throughout.
Namespace common.contracts
''' <summary>
''' Holds more names than bits: from _DEBUGACTIV2 on, names take the powers of two from 2^16 to 2^62
''' in turn and then start again at 2^16, nine runs in all. A bit test for one such name also
''' succeeds for every other name with the same value, and ToString or Enum.GetName for such a value
''' may return any of the names sharing it.
''' </summary>
Public Enum XPtraceSysDebug As Long
    ''' <summary>
    ''' As a Long, -1 has all 64 bits set, so And-ing it with any member returns that member and
    ''' Or-ing anything into it leaves -1.
    ''' </summary>
    SysNoDebugging = -1
    ''' <summary>
    ''' 0 is also the value of an unassigned variable; And with 0 always yields 0, so this member
    ''' can be matched only by equality, never by a bit test.
    ''' </summary>
    SysPermanentDebugging = 0L
    SysFktCounter = 1L
    ''' <summary>
    ''' Written without the L suffix, 2 here and 8 and 16 below are Integer literals widened to the
    ''' Long underlying type, with the same value.
    ''' </summary>
    SysIO = 2
    SysErr = 4L
    SysFKT_In = 8
    SysFKT_Out = 16
    ' Named by callers in other parts; one bit each, so TraceOnlySysDebug filters them by bit test (those added or filtered by callers share their bit with no other).
    C_INIT_DEBUG = 32L
    C_EXCEPTION_DEBUG = 64L
    GCLTRACE_SUB_OUT = 128L
    GCLTRACE_PRINTRESULT = 256L
    XPTrace_Aufruf = 512L
    XPTrace_Methoden_Aufruf = 1024L
    XPTrace_Ergebnis = 2048L
    XPTrace_Systemgrenze = 4096L
    DebugError = 8192L
    DebugWarning = 16384L
    DebugInfo = 32768L
    ''' <summary>
    ''' First name of the repeating run: 65536 is bit 16, and each following line doubles the value
    ''' up to DebugNiveau16 = 2^62.
    ''' </summary>
    _DEBUGACTIV2 = 65536L
    _error12_ = 131072L
    _functionEnter_ = 262144L
    _functionExit_ = 524288L
    _KritischerFehler = 1048576L
    _XPTrcRADError = 2097152L
    _XPTrcRADMonitor = 4194304L
    Abbruch = 8388608L
    Ablauf = 16777216L
    AccessCheck = 33554432L
    acthouse1 = 67108864L
    acthouse2 = 134217728L
    acthouse3 = 268435456L
    ''' <summary>
    ''' All is the single bit 2^29 and Alles the single bit 2^30; neither combines other members,
    ''' unlike SysNoDebugging = -1.
    ''' </summary>
    All = 536870912L
    Alles = 1073741824L
    ''' <summary>
    ''' 2^31, the first value beyond the Integer range; converting it or any larger member to
    ''' Integer raises an OverflowException while overflow checks are on, as they are by default.
    ''' </summary>
    Allgemein = 2147483648L
    Anfang = 4294967296L
    Api = 8589934592L
    ApiExit = 17179869184L
    Application = 34359738368L
    Austritt = 68719476736L
    BasicError = 137438953472L
    Bit2 = 274877906944L
    cDebugEntry = 549755813888L
    cDebugErrors = 1099511627776L
    Channel = 2199023255552L
    cKERN = 4398046511104L
    CLBASE_SYS_ENTRYEXIT = 8796093022208L
    CLBASE_SYS_ERROR = 17592186044416L
    CLBASE_SYS_PERFORMANCE = 35184372088832L
    CLOSED = 70368744177664L
    clsERR = 140737488355328L
    cmnt = 281474976710656L
    Construct = 562949953421312L
    ConstructorMonitor = 1125899906842624L
    CREATION = 2251799813685248L
    Critical = 4503599627370496L
    Debug = 9007199254740992L
    Debug2 = 18014398509481984L
    Debug4 = 36028797018963968L
    DEBUG_DEBUG_MESSAGE = 72057594037927936L
    DEBUG_TOOL_MESSAGE = 144115188075855872L
    DebugAlarm = 288230376151711744L
    Debugfn = 576460752303423488L
    Debugging = 1152921504606846976L
    DebugMsgBox = 2305843009213693952L
    ''' <summary>
    ''' 2^62 is the highest bit any member uses; bit 63, the sign bit of Long, is set only in
    ''' SysNoDebugging = -1.
    ''' </summary>
    DebugNiveau16 = 4611686018427387904L
    ''' <summary>
    ''' The second run starts here: DebugNiveau4 = 65536 equals _DEBUGACTIV2, DebugNiveau8 equals
    ''' _error12_, and so on line by line, 47 lines apart.
    ''' </summary>
    DebugNiveau4 = 65536L
    DebugNiveau8 = 131072L
    [DELEGATE] = 262144L
    DELEGATEX = 524288L
    Detail = 1048576L
    Display = 2097152L
    Dispose = 4194304L
    DL_NEW = 8388608L
    dMONITOR = 16777216L
    DMSDocSource = 33554432L
    DMSDocSource_legacy = 67108864L
    DMSG_AboveNormal = 134217728L
    DMSG_ENTER_LEAVE = 268435456L
    DMSG_ERROR = 536870912L
    DS_ERROR = 1073741824L
    DS_MONITOR = 2147483648L
    EAkte = 4294967296L
    Eintritt = 8589934592L
    Ende = 17179869184L
    Enter = 34359738368L
    EnterFunction = 68719476736L
    Ereignisse = 137438953472L
    err = 274877906944L
    ErrOccured = 549755813888L
    ''' <summary>
    ''' Brackets let the reserved word Error serve as a member name; [DELEGATE], [Exit] and
    ''' [Function] do the same.
    ''' </summary>
    [Error] = 1099511627776L
    Error_Report = 2199023255552L
    ErrorLevel = 4398046511104L
    errors = 8796093022208L
    eSysError = 17592186044416L
    eSysInOut = 35184372088832L
    eSysInOutDetails = 70368744177664L
    Exception = 140737488355328L
    ExceptionErr = 281474976710656L
    exceptionhandling = 562949953421312L
    ExceptionListing = 1125899906842624L
    Exceptions = 2251799813685248L
    Execute = 4503599627370496L
    Exeptions = 9007199254740992L
    [Exit] = 18014398509481984L
    EXITEVENT = 36028797018963968L
    ExitFunction = 72057594037927936L
    ExitMethods = 144115188075855872L
    Exits = 288230376151711744L
    Fatal = 576460752303423488L
    Fehler = 1152921504606846976L
    FehlerContinue = 2305843009213693952L
    ''' <summary>
    ''' End of the second run at 2^62; Fertig on the next line restarts at 65536 for the third run.
    ''' </summary>
    Fehlermeldungen = 4611686018427387904L
    Fertig = 65536L
    fFlow = 131072L
    fIn = 262144L
    fkt = 524288L
    fktend = 1048576L
    FLAG_EXCEPTION = 2097152L
    FlowAnalysis = 4194304L
    fMessages = 8388608L
    FormClosed = 16777216L
    fOut = 33554432L
    fReturn = 67108864L
    FuncIn = 134217728L
    FuncOut = 268435456L
    [Function] = 536870912L
    FUNCTION_CALLED = 1073741824L
    FUNCTION_RETURN = 2147483648L
    FunctionCall = 4294967296L
    FunctionEnterLeaveMessages = 8589934592L
    FunctionExit = 17179869184L
    FunctionIn = 34359738368L
    FunctionLeave = 68719476736L
    FunctionLeaveMessages = 137438953472L
    FunctionOut = 274877906944L
    functionresults = 549755813888L
    Functions = 1099511627776L
    Funktion = 2199023255552L
    FunktionEnde = 4398046511104L
    GCLTRACE_SUB_IN = 8796093022208L
    GCLTRACE_TRACE_FEHLER = 17592186044416L
    GDA = 35184372088832L
    generic = 70368744177664L
    HapiAufrufe = 140737488355328L
    I_XCOMAutomation_Property = 281474976710656L
    Info = 562949953421312L
    INITEVENT = 1125899906842624L
    InMethod = 2251799813685248L
    InternAktualisierung = 4503599627370496L
    IsTH = 9007199254740992L
    IsVier = 18014398509481984L
    jCode = 36028797018963968L
    Konstruktoron = 72057594037927936L
    kritisch = 144115188075855872L
    Leave = 288230376151711744L
    LeaveFn = 576460752303423488L
    leaveFunction = 1152921504606846976L
    LeaveMeth_Ext1 = 2305843009213693952L
    Level1 = 4611686018427387904L
    ''' <summary>
    ''' Fourth run: Level2 = 65536 shares bit 16 with _DEBUGACTIV2, DebugNiveau4 and Fertig.
    ''' </summary>
    Level2 = 65536L
    Low = 131072L
    M41B = 262144L
    manuelleAktion = 524288L
    MeldungAlles = 1048576L
    MeldungEinzeln = 2097152L
    MemoText = 4194304L
    MethEnter = 8388608L
    MethLeave = 16777216L
    Method_Catch = 33554432L
    Method_Enter = 67108864L
    Method_Exit = 134217728L
    Method_Leave = 268435456L
    MethodenEnd = 536870912L
    Methodenfehler = 1073741824L
    MethodenStart = 2147483648L
    MethodEntry = 4294967296L
    MethodExit = 8589934592L
    monitor = 17179869184L
    monitor_exit = 34359738368L
    MonitorDebugInfos = 68719476736L
    Monitormeldungen = 137438953472L
    MonitorReportEvents = 274877906944L
    New_ObjForm = 549755813888L
    NewOperator = 1099511627776L
    ''' <summary>
    ''' None is bit 41, 2199023255552, not 0; a mask with no flags set equals SysPermanentDebugging,
    ''' so an equality test against None does not detect an empty mask.
    ''' </summary>
    None = 2199023255552L
    Normal = 4398046511104L
    Nur_Fehler = 8796093022208L
    object_instanz = 17592186044416L
    ObjectCreationDestruction = 35184372088832L
    OpenConnection = 70368744177664L
    Outline = 140737488355328L
    OutMethod = 281474976710656L
    Params = 562949953421312L
    PERFORMANCE = 1125899906842624L
    PError = 2251799813685248L
    pGenericMethodCallWithParam = 4503599627370496L
    pGenericMethodCallWithParamEnd = 9007199254740992L
    PLHalter = 18014398509481984L
    PLHalterError = 36028797018963968L
    PMonitor = 72057594037927936L
    prError = 144115188075855872L
    PReturn = 288230376151711744L
    PRINT_ERRORS = 576460752303423488L
    prMarker10 = 1152921504606846976L
    prMarker8 = 2305843009213693952L
    Procedure_Begin = 4611686018427387904L
    Procedure_End = 65536L
    ProcedureEnd = 131072L
    ProcedureStart = 262144L
    ProcEnter = 524288L
    Process = 1048576L
    Process_Detailed = 2097152L
    ProgramError = 4194304L
    ProtFuncEnter = 8388608L
    ProtFuncQuit = 16777216L
    Prozeduraufruf = 33554432L
    RA_DEBUG_SOFTERROR = 67108864L
    RA_TVP_NOTARIAT = 134217728L
    RADBGALL = 268435456L
    RADBGERR = 536870912L
    RADBGTXBS = 1073741824L
    RADebugApiAufrufError = 2147483648L
    RADebugApiParameter = 4294967296L
    RADebugApiParameterResult = 8589934592L
    RADebugException = 17179869184L
    RADebugFENTRY = 34359738368L
    RADebugFlagERROR = 68719476736L
    RADebugFlagMONITOR_EVENTS = 137438953472L
    RADebugFlagSHOW_FUNCTION = 274877906944L
    RADebugFormEvents = 549755813888L
    RADebugFormNew = 1099511627776L
    RADebuggErrors = 2199023255552L
    RADebugSubViewAusgaben = 4398046511104L
    RADebugSysFunctions = 8796093022208L
    RAMain = 17592186044416L
    RATRACE_Datenbank = 35184372088832L
    RATraceDatabaseAccess = 70368744177664L
    RATraceException = 140737488355328L
    RATraceFuncOut = 281474976710656L
    RATraceFunctionBody = 562949953421312L
    RATraceModes = 1125899906842624L
    RATraceSystemCalls = 2251799813685248L
    rdfMonitor = 4503599627370496L
    rdfMonitorReturn = 9007199254740992L
    Reflection = 18014398509481984L
    Result = 36028797018963968L
    ReturnValue = 72057594037927936L
    rllMonitorError = 144115188075855872L
    rllMonitorMethod = 288230376151711744L
    rllMonitorRetVal = 576460752303423488L
    Routinen = 1152921504606846976L
    ROUTINENENDE = 2305843009213693952L
    Routines = 4611686018427387904L
    ''' <summary>
    ''' Sixth run, after the fifth that began at Procedure_End: rtError = 65536, rtFuncEnd = 131072,
    ''' rtFuncFlow = 262144, and onward.
    ''' </summary>
    rtError = 65536L
    rtFuncEnd = 131072L
    rtFuncFlow = 262144L
    rxpErrorStats = 524288L
    rxpInstance = 1048576L
    rxpResValue = 2097152L
    schr = 4194304L
    Schritt = 8388608L
    scope_funcIn = 16777216L
    scope_funcOut = 33554432L
    SHOWEVENTS = 67108864L
    ShowFormsProtected = 134217728L
    SHOWMETHODCALLS = 268435456L
    SpecialRoutineMethodsIn = 536870912L
    SpecialRoutineMethodsOut = 1073741824L
    SPRACHFRAMEWORK_TA = 2147483648L
    Starte = 4294967296L
    sub_load = 8589934592L
    sub_unload = 17179869184L
    SyncOutput = 34359738368L
    sys_Frame = 68719476736L
    sys_Frame_End = 137438953472L
    sysDbgPrinting = 274877906944L
    sysDbgPrinting_out = 549755813888L
    SysDebug = 1099511627776L
    SysDebugClassReturn = 2199023255552L
    SysDebugCreateDestroy = 4398046511104L
    SysDebugError = 8796093022208L
    SYSERROR = 17592186044416L
    SYSEVENTS = 35184372088832L
    SYSLOG_EXCEPTIONS = 70368744177664L
    SysPrint = 140737488355328L
    SysPrintEnde = 281474976710656L
    SysPrintError = 562949953421312L
    SYSRETURN = 1125899906842624L
    systemfunktionen = 2251799813685248L
    tdfWarning = 4503599627370496L
    TE_DmsDataSourceLowLowlevel = 9007199254740992L
    TE_FunctionIn = 18014398509481984L
    TE_FunctionOut = 36028797018963968L
    Test2 = 72057594037927936L
    TestCode = 144115188075855872L
    TEXT_MESSAGES = 288230376151711744L
    TnQuerys = 576460752303423488L
    TnRoutines = 1152921504606846976L
    ''' <summary>
    ''' Trace is 2^61, the same value as DebugMsgBox, FehlerContinue, LeaveMeth_Ext1, prMarker8,
    ''' ROUTINENENDE, xpDebugFuncOut and XPTRACESYSTEM, so setting any one of these eight in a mask
    ''' makes a bit test for each of the others succeed.
    ''' </summary>
    Trace = 2305843009213693952L
    trace_Begin = 4611686018427387904L
    ''' <summary>
    ''' Seventh run from trace_End = 65536; the eighth begins at XPEvent and the ninth at
    ''' XPtraceWordflow, both again 65536.
    ''' </summary>
    trace_End = 65536L
    TRACE_ENTRY_EXIT = 131072L
    TRACE_EXIT = 262144L
    TRACE_LEVEL = 524288L
    TRACE_WARNING = 1048576L
    trace_WindowApplication = 2097152L
    Traceausgabe = 4194304L
    TraceDataContainer = 8388608L
    TraceEnter = 16777216L
    TraceEntry = 33554432L
    TraceException = 67108864L
    TraceExit = 134217728L
    TRACEIN = 268435456L
    TRACEINTERNAL = 536870912L
    TraceLeave = 1073741824L
    TraceMethod = 2147483648L
    TRACEOUT = 4294967296L
    TRACERROR = 8589934592L
    TRC_ERRS = 17179869184L
    TRC_PRDL = 34359738368L
    TRC_RETVAL = 68719476736L
    trcFlgLOADSAVE = 137438953472L
    trcFlgRUNTIME = 274877906944L
    TVP = 549755813888L
    TVP_AV_FUNCTION = 1099511627776L
    TVP_AV_RETURN_VALUES = 2199023255552L
    TVP_AV_SYS_CALL = 4398046511104L
    TVPDetail = 8796093022208L
    TypeXPtraceExceptionsConst = 17592186044416L
    Um_Err_C = 35184372088832L
    Um_Err_E = 70368744177664L
    Um_Err_H = 140737488355328L
    VariableDump = 281474976710656L
    XP_IOF_FILE_IO_INSERTED = 562949953421312L
    XP_IOF_LOCAL_DEBUG_1 = 1125899906842624L
    XP_IOF_LOCAL_DEBUG_3 = 2251799813685248L
    XP_SYSDEBUG_INST = 4503599627370496L
    XPbusinessLayer = 9007199254740992L
    XPdataLayer = 18014398509481984L
    XPDebug2 = 36028797018963968L
    XPDebug3 = 72057594037927936L
    XPDEBUG_Enter = 144115188075855872L
    XPDEBUG_Leave = 288230376151711744L
    xpDebugError = 576460752303423488L
    xpDebugFuncIn = 1152921504606846976L
    xpDebugFuncOut = 2305843009213693952L
    XPDebugSonstige = 4611686018427387904L
    XPEvent = 65536L
    Xpf = 131072L
    XpfResult = 262144L
    xpIFUserDebug = 524288L
    XPME_TVP_USR3 = 1048576L
    xpmError = 2097152L
    xpmMonitor = 4194304L
    xpmTrace = 8388608L
    xpsdnew = 16777216L
    XPSysDebug = 33554432L
    XPT_FUNCTION = 67108864L
    XPT_INSIDE = 134217728L
    XPT_Prozedur = 268435456L
    XPT_SYSTEM = 536870912L
    XPTERROR = 1073741824L
    XPTrace_Ende_Methode = 2147483648L
    XPTRACE_FILE = 4294967296L
    XPTRACE_GETMILLISECOND = 8589934592L
    XPtrace_Kritische_Debugzustaende = 17179869184L
    XPTRACE_REFLECTION = 34359738368L
    XPTRACEASSEMBLYQUICKWATCH = 68719476736L
    XPtraceDB_DebugSR = 137438953472L
    XPtraceDB_PrivateFunction = 274877906944L
    XPtraceDB_UserSR = 549755813888L
    XPTraceDetailed = 1099511627776L
    XPTraceError = 2199023255552L
    XPtraceErrorMessages = 4398046511104L
    XPtraceERRORS = 8796093022208L
    XPtraceException = 17592186044416L
    XPtraceExceptions = 35184372088832L
    XPTraceFuncIn = 70368744177664L
    XPTraceFuncOut = 140737488355328L
    XPtraceFunctionCalls = 281474976710656L
    XPtraceNetzdetails = 562949953421312L
    XPtracePlausCheck = 1125899906842624L
    XPTraceProcedure = 2251799813685248L
    XPTraceProcedureExit = 4503599627370496L
    XPTraceRoutineEndDetailed = 9007199254740992L
    XPtraceSR_PrivateFunction = 18014398509481984L
    XPtraceSR_PublicFunction = 36028797018963968L
    XPtraceSysDebug04 = 72057594037927936L
    XPtraceSysDebug05 = 144115188075855872L
    XPtraceSysDebugBegin = 288230376151711744L
    XPtraceSysDebugEnd = 576460752303423488L
    XPtraceSysDebugError = 1152921504606846976L
    XPTRACESYSTEM = 2305843009213693952L
    XPtraceSytem_Error = 4611686018427387904L
    XPtraceWordflow = 65536L
    xptResizeBegin = 131072L
    xptResizeEnd = 262144L
    XpTsSysMonitor = 524288L
    xptStatusLines = 1048576L
    XPTxbClient = 2097152L
    XPTxbExport = 4194304L
    XPTxbServer = 8388608L
    XXP_Executions = 16777216L
    ''' <summary>
    ''' Last member, 2^25, ends the ninth run; bits 2^16 to 2^25 therefore carry nine names each and
    ''' bits 2^26 to 2^62 eight.
    ''' </summary>
    XXP_Exit = 33554432L
End Enum
''' <summary>
''' Bits 0 to 25 name modules, one bit each, so a mode can switch several on with Or; NoDebugging =
''' 0 is the value of an unassigned variable.
''' </summary>
Public Enum XPtraceAssemblyDebug As Long 'Debugmode setzen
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
    ''' <summary>
    ''' Termine is 2^25, the highest single bit; the caller-named members below count on from it one
    ''' by one.
    ''' </summary>
    Termine = 33554432L
    ' Named by callers in other parts.
    _Default_
    ''' <summary>
    ''' _Default_ just above is 33554433, Termine Or DebugUI, and this member is 33554434, Termine
    ''' Or ModRAMain_Trace; none of the appended values is a single bit, so an And test with one of
    ''' them checks Termine plus whichever low bits the count sets.
    ''' </summary>
    _XPTrcRADMonitorSammelTrace
    AssemblyComponent
    AssemblyGUI
    ClassStart
    CLBASE_ASS_XPTRACELOG
    clsTrace
    DEBUG_CLS_FKTN
    DEBUG_DATABASELAYER
    debug_logOut
    DEBUG_PRINT_TICKET_MODIFIER
    DEBUG_TVP
    DEBUGMODE
    DL_NEW_OBJECT
    DMS
    DocumentManager
    Dropbox
    eAssOutput
    EmbeddingCent_EMBEDDING_CENT_OEM
    EVersand
    fAutoTimed
    FORM
    FormLib
    fUntimed
    GenericOutput
    [Global]
    gras_dbg_all
    IensDebug
    Imageconverter
    ImAktuellemInstanzVerzeichnis
    IsEins
    ktvbriefverwaltung
    KurzBrief
    Log4Net
    ''' <summary>
    ''' MAX is 33554467, Termine Or KleineAssembys_Trace Or ModRAMain_Trace Or DebugUI, and Maximum
    ''' is one more; neither is the largest member, which is XPTvpKurzbrief = 33554519.
    ''' </summary>
    MAX
    Maximum
    mdl_WDM
    modulestm
    ''' <summary>
    ''' NotSet is 33554471, not 0; only NoDebugging holds 0.
    ''' </summary>
    NotSet
    Output
    PrintFile
    RA_TEXTVERARBEITUNG
    RADebugFlag
    RADebugMethodenparameterEigeneAssembly
    RAEBriefNeu
    RaiKurzBrief
    RARegister
    RAWVListeSQL
    Reserved11
    RFU2
    rllTextverarbeitung
    rxpOut
    Stammdaten
    Start
    STARTUP
    SysSliderMessage
    Textverarbeitung
    TextverarbeitungUiFehler
    tkalk
    trace_WindowsManager
    ''' <summary>
    ''' TraceIsEnabled is 33554493, which an And test reads as Termine plus the module bits 1, 4, 8,
    ''' 16 and 32, not as a switch of its own.
    ''' </summary>
    TraceIsEnabled
    traceOutputInterface
    TraceRAAktenSql
    TVP
    TVP_AV_EPORTO
    TvpNeu
    UserInterface
    WDM
    WDMVars
    Word
    XP_ASSEMBLY
    xpAssemblyDruckdateiLaden
    XPAssemblyMask
    xpDebugFuncArgOut
    XPFormTracing
    xpmAKTSUCH
    XPTrace1
    XPTRACE_EPORTO
    XPTrace_Tools
    XPtraceASM_UserSR
    XPTraceAssWDM
    XPTraceBreakOnEnter
    XPtraceFormCalls
    XPTracePrintfF3
    XPtraceUI
    XpTsAssemblyAlerts
    ''' <summary>
    ''' XPTvpKurzbrief, 33554519, is the largest value; a name appended after it would take
    ''' 33554520.
    ''' </summary>
    XPTvpKurzbrief
End Enum
End Namespace
