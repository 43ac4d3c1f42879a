' Contract for a file browser with a selectable Filter mode and a way to open files passed as an
' ArrayList.
Imports Selvolio.Central.UI.EAFileBrowser

Public Interface ITVNewFileBrowser

#Region "Eigenschaften"
    Enum Filter
        All
        openDokument
        Autopilot
        Schriftfeld
    End Enum
    Property oFilter() As Filter
#End Region

#Region "Methoden"
    Sub StartFileAusSpeicherpaketFur(arrFiles As ArrayList)
#End Region

End Interface
