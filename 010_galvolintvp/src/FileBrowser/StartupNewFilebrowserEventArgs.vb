' File-browser startup arguments that add nothing to TVP_StartupEventArgs.
Imports galvolin.tvp
Namespace Global.FileBrowser
Public Class StartupNewFilebrowserEventArgs
    Inherits galvolin.tvp.TVP_StartupEventArgs

#Region "Member"


#End Region
End Class
End Namespace
