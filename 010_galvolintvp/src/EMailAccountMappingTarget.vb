' Lists the targets an e-mail account can map to, with None as the zero default.
Imports System.Windows.Forms
Imports Selvolio.Central.GlobalDefinitions
Imports System.Web.Services.Protocols
Imports talrevik.central.routines
Imports talrevik.central.trace.utility
Imports Selvolio.Central.Ui.Dialogs
Imports Selvolio.Central.EVersand

Public Enum EMailAccountMappingTarget
    None
    EPostfach
    EPostkorb
End Enum
