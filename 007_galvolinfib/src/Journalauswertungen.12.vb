' Declares four delegate signatures in Journalauswertungen for reporting a long run: start a
' progress range, move its value, end it, and show a status text.
Imports Newtonsoft.Json
Imports talrevik.business.finanzbuchhaltung
Imports talrevik.business.math.financial
Imports talrevik.business.stammdaten
Imports talrevik.business.windowsdatamanager
Imports talrevik.central.database.tier
Imports talrevik.central.global.definitions
Imports talrevik.central.routines
Imports talrevik.stm
Imports talrevik.stm.Sachbearbeiter

Partial Public Class Journalauswertungen

    ''' <summary>
    ''' progValue gives the starting position inside the range from progMin to progMax.
    ''' </summary>
    Public Delegate Sub starteProgressEventHandler(ByVal progMin As Integer, ByVal progMax As Integer, ByVal progValue As Integer)
    Public Delegate Sub ZeigeProgressEventHandler(ByVal progValue As Integer)
    Public Delegate Sub beendeProgressEventHandler()
    Public Delegate Sub zeigeStatustextEventHandler(ByVal wasWirdbearbeitet As String)


End Class
