' Declares the services an implementing host supplies to this library: messaging with fixed
' caption texts, window and status-bar handling, read access to the open document, and a central
' error sink. Only signatures are fixed here, so every behaviour, including which captions appear,
' lies with the implementer. Other interfaces in this library depend on it only through these
' members.
Imports Selvolio.Central.UI.EAFileBrowser
Imports Selvolio.Legacy.Interface
Imports Selvolio.Central.Documents.Channels

Public Interface ITVFunktionen

    '#################################################
    '# Meldungen
    '#################################################
    ReadOnly Property MSG_INTERFACE_INFORMATION() As String
    ReadOnly Property MSG_INTERFACE_QUESTION() As String
    ReadOnly Property MSG_INTERFACE_ERROR() As String

    '#################################################
    '# Methoden für Eigenschaften (Init)
    '#################################################
    Sub LeseDruckschemata(ByVal oDruckschemata As Dictionary(Of String, String))

    '#################################################
    '# Zentrieren eines Fensters (Init)
    '#################################################
    Sub CenterDialog(ByVal oFrmInputBox As System.Windows.Forms.Form)

    '#################################################
    '# Meldungsfenster anzeigen
    '#################################################
    Function ShowMessageBox(ByVal sTitel As String, ByVal sMessage As String, Optional ByVal Style As MsgBoxStyle = MsgBoxStyle.Information) As MsgBoxResult

    '#################################################
    '# Statusbar von RAE erreichen
    '#################################################
    Sub wrSetStatusBarText(ByVal sText As String)

    ''' <summary>
    ''' wrGibAnzahlSeiten and wrGetDokumentVariable read from the host's current document, so they
    ''' depend on one being open there.
    ''' </summary>
    Function wrGibAnzahlSeiten() As Integer
    Function wrGetDokumentVariable(ByVal sVarName As String) As String
    ''' <summary>
    ''' ex is optional and defaults to Nothing, so a caller can report just the source name.
    ''' </summary>
    Sub GenerateError(ByVal sVerursacher As String, Optional ByVal ex As Exception = Nothing)
    Function bAltGr() As Boolean
    ''' <summary>
    ''' Returns Object, so callers must check the runtime type of what comes back.
    ''' </summary>
    Function PrüfeAufAbschriftenPlatzhalter() As Object

End Interface
