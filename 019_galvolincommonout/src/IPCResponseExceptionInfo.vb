' Copies an exception's type name, source, message and stack trace into plain string properties,
' recursing through the inner exception chain, so the data can be serialized with an IPCRequest.
' getException turns that chain back into nested RAOutputRemoteException objects.
Imports galvolin.common.contracts.Exceptions

Public Class IPCResponseExceptionInfo
  Public Property TheClassName() As String
  Public Property TheSource() As String
  Public Property TheMessage() As String
  Public Property TheStackTrace() As String
  Public Property TheInnerException() As IPCResponseExceptionInfo

  ''' <summary>
  ''' Initializes a new instance of the ApplicationException class.
  ''' </summary>
  Public Sub New()
    reset()
  End Sub

  ''' <summary>
  ''' Creates a new ApplicationException instance
  ''' </summary>
  Public Sub New(ByVal ex As Exception)
    setException(ex)
  End Sub

  ''' <summary>
  ''' Resets first, so a Nothing argument leaves all strings empty and no stale values remain.
  ''' </summary>
  Public Sub setException(ByVal ex As Exception)
    reset()
    If Not ex Is Nothing Then
      With ex
        TheClassName = .GetType().ToString
        TheSource = .Source
        TheMessage = .Message
        TheStackTrace = .StackTrace
        If Not (.InnerException Is Nothing) Then
          TheInnerException = New IPCResponseExceptionInfo(.InnerException)
        End If
      End With
    End If
  End Sub

  Public Function getException() As RAOutputRemoteException
    Return New RAOutputRemoteException(Me, createInnerException(Me.TheInnerException))
  End Function

  ''' <summary>
  ''' Mirrors setException: each info level becomes one exception whose inner exception is built
  ''' from the next level, ending with Nothing.
  ''' </summary>
  Private Function createInnerException(inner As IPCResponseExceptionInfo) As RAOutputRemoteException
    If Not inner Is Nothing Then
      Return New RAOutputRemoteException(inner, createInnerException(inner.TheInnerException))
    End If

    Return Nothing
  End Function

  Private Sub reset()
    TheClassName = String.Empty
    TheSource = String.Empty
    TheMessage = String.Empty
    TheStackTrace = String.Empty
    TheInnerException = Nothing
  End Sub

End Class
