''' <summary>
''' Declares a resubmission list: Fill returns items under cFilter and reports through start,
''' progress and end events.
''' </summary>
Public Interface iWiedervorlageliste

    Event Progress(ByVal iValue As Integer)
    Event Starteprogress(ByVal sMeldungsText As String, ByVal iMaxValue As Integer)
    Event BeendeProgress()
    Property cFilter() As clsFilter
    Function Fill() As List(Of clsWiedervorlagenlisteItem)
End Interface
