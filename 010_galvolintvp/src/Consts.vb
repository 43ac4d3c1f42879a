''' <summary>
''' Holds the relative outgoing message folder path, ending in a backslash.
''' </summary>
Module Consts

    Public Const EgvpDefaultDir As String = "EGVP_Ausgang\" & "Nachrichten\"

End Module
