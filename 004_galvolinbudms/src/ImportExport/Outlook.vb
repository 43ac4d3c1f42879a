Namespace ImportExport
    ''' <summary>Outlook mails kept in the DMS.</summary>
    Public NotInheritable Class Outlook
        ''' <summary>
        ''' Whether mails stored whole (as Outlook BLOB documents) are indexed for the full-text search:
        ''' 32EloAkt.INI [Optionen] OutlookMailBLOBDocumentIndexing=1.
        ''' </summary>
        Public Shared Function IsOutlookMailBLOBDocumentIndexingActive() As Boolean
            Return Main.Settings.RAGetProfileBoolean("Optionen", "OutlookMailBLOBDocumentIndexing", False, Main.Settings.g_sEloAktIni)
        End Function
    End Class
End Namespace
