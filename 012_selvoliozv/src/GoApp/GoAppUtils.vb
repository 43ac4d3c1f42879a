' Sends a file through the GO document channel for an address and reports whether that channel
' took it, and tells whether the send feature is available. SendFile logs each stage, so a failure
' shows up in the log as well as in the False result.
Imports Selvolio.ZV.Akten
Imports Selvolio.ZV.Core
Imports Selvolio.Central.Documents.Channels

Namespace GoApp

    Public Class GoAppUtils

        Public Shared Function SendFile(ByVal toAddress As Integer?, ByVal subject As String, ByVal filename As String) As Boolean
            Dim adr As Integer
            ' A missing address becomes 0 before the channel settings are looked up.
            If toAddress Is Nothing Then
                adr = 0
            Else
                adr = toAddress.Value
            End If
            Dim log = LibFactory.GetLogger
            log.DebugFormat("GoAppUtils.SendFile: Adressnummer {0}, Subjekt {1}, Datei {2}", toAddress, subject, filename)
            Dim res As DocumentChannel = DocumentChannel.Unresolved

            Dim func As New Selvolio.Central.Documents.Channels.Functions
            func.GetChannelSetting(adr)
            ' Set after GetChannelSetting, so whatever that call loaded, the selection handed on
            ' is GO.
            func.SelectedChannels = DocumentChannel.GO
            func.SetProperty("Subject", subject)
            func.SetProperty("ShowGoDialog", True)
            ' An exception is only logged, and res stays Unresolved, so the method returns False.
            Try
                log.DebugFormat("GoAppUtils.SendFile: SendFile({0})", filename)
                res = func.SendFile(filename)
            Catch ex As Exception
                log.Error(ex.Message, ex)
            End Try
            ' True only when SendFile reports GO back.
            Dim result As Boolean = res = DocumentChannel.GO
            log.DebugFormat("GoAppUtils.SendFile: {0}..", If(result, "OK", "failed"))
            Return result
        End Function

        ''' <summary>
        ''' Wenn die Senden GO Funktion aktiviert/eingerichtet ist.
        ''' </summary>
        Public Shared Function IsGoAppEnabled() As Boolean
            Dim result As Boolean = False
            ' Enabled when the data path is active; otherwise the data pool setting decides.
            If ZvUtils.IsDatPathActive Then
                result = True
            Else
                result = ZvUtils.IsDataPoolPlus
            End If
            Return result
        End Function

        ''' <summary>
        ''' Bezeichnung der GO App.
        ''' </summary>
        Public Shared ReadOnly Property GoAppBezeichnung As String
            Get
                Return "Kanzlei App"
            End Get
        End Property

    End Class
End Namespace
