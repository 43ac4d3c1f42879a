''' <summary>Access to the registry failed (RARegistry, RAclsRegistry).</summary>
Public Class RARegistryException
    Inherits Exception

    Public Sub New(message As String)
        MyBase.New(message)
    End Sub

    Public Sub New(message As String, innerException As Exception)
        MyBase.New(message, innerException)
    End Sub
End Class

''' <summary>The workstation's or user's settings could not be read at start (RAReadPlatz_Benutzerini).</summary>
Public Class RAReadPlatzBenutzerIniException
    Inherits Exception

    Public Sub New(message As String, innerException As Exception)
        MyBase.New(message, innerException)
    End Sub
End Class

''' <summary>An INI file could not be read.</summary>
Public Class RAIniException
    Inherits Exception

    Public Sub New(message As String, innerException As Exception)
        MyBase.New(message, innerException)
    End Sub
End Class

''' <summary>The subscription web service (abo_funcs) refused or failed a request.</summary>
Public Class AboFuncsException
    Inherits Exception

    Public Sub New(message As String)
        MyBase.New(message)
    End Sub

    Public Sub New(message As String, innerException As Exception)
        MyBase.New(message, innerException)
    End Sub
End Class
