' Keeps the public surface of the print-file numbering helper, which is marked obsolete, without
' doing any numbering work. Each method only resets its ByRef outputs and writes an "OBSOLETE"
' trace line when system debug flag 4 is on. Because the functions never assign a result, callers
' get the type default: Nothing for the string functions and 0 for DDNummer_GetNextDD. The trace
' object is created in the constructor and used by all three methods.
Imports galvolin.common.contracts

''' -----------------------------------------------------------------------------------------------
''' <summary>Allgemeine Konstanten und Funktionen für Perseus, Vesta, Adressen, Textsystem</summary>
''' -----------------------------------------------------------------------------------------------
<Obsolete("In neue DLL Selvolio.Office.Druckdateien verschoben (Klasse: DruckdateiNummer).")>
Public Class xAllgemein


#Region "Konstanten DDNr-Datei"
    ''' <summary>Aktion "DDNr-Datei LÖSCHEN" für DDNummer_Cache</summary>
    Public Enum eDDNummerCache
        ''' <summary>
        ''' Numbering starts at 1, so 0 is not a valid action.
        ''' </summary>
        eDC_CLEAR = 1 ' löschen
        eDT_RESTORE   ' DDNr-Datei HolenREStore
        eDT_SAVE      ' DDNr-Datei Senden
    End Enum

    ''' <summary>DDNrs pro Typ</summary>
    ''' <remarks>None RTF DOC DOCX Auto</remarks>
    Public Enum eDDNummerType
        ''' <summary>
        ''' The following members take the next values: DOC 2, DOCX 3, alle 4 and ODT 5.
        ''' </summary>
        eDT_RTF = 1 '       - - x -
        eDT_DOC '           - x - -
        eDT_DOCX '          aber auch None RTF DOCX Auto :-)
        eDT_alle
        eDT_ODT
    End Enum

    ''' <summary>
    ''' Defaults to requesting numbers of every type.
    ''' </summary>
    Public DDNummer_DocType As eDDNummerType = eDDNummerType.eDT_alle ' welche DDNummer holen//


#End Region

#Region "PRIVATER Konstruktor/Destruktor"
    Private oXPTrace As common.xptrace.XPTrace ' WinTrace fuer Demo-Version
    Private Sub Class_Initialize_Renamed()
        ' The trace is registered under the class name with a fixed assembly debug flag.
        oXPTrace = New galvolin.common.xptrace.XPTrace("xAllgemein", CType(128, XPtraceAssemblyDebug))
        If oXPTrace.RADebugFlag Then oXPTrace.Monitor("New")
    End Sub
    Public Sub New()
        Call Class_Initialize_Renamed()
    End Sub

    'Destruktor
    Private Sub Class_Terminate_Renamed()
        ' Dispose runs only if the constructor created the trace object.
        If oXPTrace IsNot Nothing Then
            If oXPTrace.RADebugFlag Then oXPTrace.Monitor("Finalize")
            Call oXPTrace.Dispose()
        End If
    End Sub

#End Region

    Private sTmpDDNummerCache As String = String.Empty
    ''' <summary>DDNr-Datei LÖSCHEN, HolenREStore, Senden</summary>
    Public Function DDNummer_Cache(ByVal eAction As eDDNummerCache) As String
        ' Returns Nothing for every action value.
        If oXPTrace.RADebugFlag(CType(4, XPtraceSysDebug)) Then oXPTrace.Monitor("DDNummer_Cache", "OBSOLETE", "In neue DLL Selvolio.Office.Druckdateien verschoben (Klasse: DruckdateiNummer).")

    End Function
    Public Function DDNummer_GetDDBody(ByVal sPath As String, ByRef sYear As String, ByRef sDDnr As String) As String
        ' Both outputs are reset to Nothing and the function returns Nothing.
        sYear = Nothing
        sDDnr = Nothing
        If oXPTrace.RADebugFlag(CType(4, XPtraceSysDebug)) Then oXPTrace.Monitor("DDNummer_GetDDBody", "OBSOLETE", "In neue DLL Selvolio.Office.Druckdateien verschoben (Klasse: DruckdateiNummer).")

    End Function
    Public Function DDNummer_GetNextDD(ByRef sFilename As String, ByRef sShortFilename As String, ByRef lDDNr As Integer, ByRef lBenutzer As Integer, Optional ByRef sDDNrBody As String = "") As Integer
        ' Every output is reset, and the function returns 0 with no number assigned.
        sFilename = Nothing
        sShortFilename = Nothing
        lDDNr = 0
        lBenutzer = 0
        sDDNrBody = Nothing
        If oXPTrace.RADebugFlag(CType(4, XPtraceSysDebug)) Then oXPTrace.Monitor("DDNummer_GetNextDD", "OBSOLETE", "In neue DLL Selvolio.Office.Druckdateien verschoben (Klasse: DruckdateiNummer).")

    End Function

End Class
