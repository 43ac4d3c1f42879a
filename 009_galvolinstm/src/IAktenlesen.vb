' Declares a reader of case files that is driven by a clsFilter and reports through the Progress
' and Found events.
Option Explicit On 
Imports talrevik.central.database
Imports talrevik.central.rm_vertrauensstellungen

Public Interface IAktenlesen
    Event Progress(ByVal iPercent As Integer, ByVal iAbsolute As Integer, ByVal sText As String)

    ''' <summary>
    ''' Because CAkte and bMatch are passed ByRef, a handler can replace the record and set the
    ''' match result.
    ''' </summary>
    Event Found(ByVal sAktenNr As String, ByRef CAkte As clsAkte, ByRef bMatch As Boolean)

    Property Filter() As clsFilter

    Function Fill() As Integer

    Property IsReading() As Boolean

End Interface
