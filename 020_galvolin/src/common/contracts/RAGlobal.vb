Namespace common.contracts

    ''' <summary>Numbers of the parameters (RADat) that the output library reads by name.</summary>
    Public Class RAGlobalDat
        ''' <summary>Parameter 283: the version entry with the development and feature switches ("#nnnnn").</summary>
        Public Const _AND_ As Integer = 283
    End Class

    ''' <summary>Trace switches that the output library tests by name.</summary>
    Public Class RAGlobalSys
        Public Const xptraceSysDebug As XPtraceSysDebug = XPtraceSysDebug.SysDebug
        Public Const xptraceSysDebugExit As XPtraceSysDebug = XPtraceSysDebug.SysDebug
    End Class

    Public Module RAGlobalConst
        ''' <summary>Parameter 272: the machine's trace settings ("f=" trace file, test switches such as "BMX").</summary>
        Public Const RA_TEMP_MACHINE_PATH As Integer = 272
    End Module
End Namespace
