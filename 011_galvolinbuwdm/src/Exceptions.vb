Namespace Exceptions
''' <summary>A failure of the WDM store.</summary>
Public Class TVMDatenGeneralException
    Inherits galvolin.common.contracts.Exceptions.RABaseException
    Public Sub New()
    End Sub
    Public Sub New(message As String, Optional innerException As Exception = Nothing)
        MyBase.New(message, innerException)
    End Sub
End Class

''' <summary>A new pool is to get a Referat that another pool already has.</summary>
Public Class TVMReferatAlreadyExistsException
    Inherits galvolin.common.contracts.Exceptions.RABaseException
    Public Sub New()
    End Sub
    Public Sub New(message As String, Optional innerException As Exception = Nothing)
        MyBase.New(message, innerException)
    End Sub
End Class

''' <summary>IsVarInMaske is called outside a BeginIsVarInMaskeCheck/EndIsVarInMaskeCheck block.</summary>
Public Class TVMIsVarInMaskException
    Inherits galvolin.common.contracts.Exceptions.RABaseException
    Public Sub New()
    End Sub
    Public Sub New(message As String, Optional innerException As Exception = Nothing)
        MyBase.New(message, innerException)
    End Sub
End Class

''' <summary>The WDM store has not been set up.</summary>
Public Class TVMNotInitializedException
    Inherits galvolin.common.contracts.Exceptions.RABaseException
    Public Sub New()
    End Sub
    Public Sub New(message As String, Optional innerException As Exception = Nothing)
        MyBase.New(message, innerException)
    End Sub
End Class

End Namespace
