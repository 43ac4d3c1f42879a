' Presents an IPCResponseExceptionInfo as a local exception, reporting the remote type name,
' message, stack trace and source instead of its own.
Imports galvolin.common.contracts.Exceptions


Public Class RAOutputRemoteException
  Inherits RAOutputException

  Public ReadOnly Property TheIPCExceptionInfo() As IPCResponseExceptionInfo
    Get
      Return _ipcExceptionInfo
    End Get
  End Property

  Protected _ipcExceptionInfo As IPCResponseExceptionInfo

  Public Sub New(ByVal ipcExceptionInfo As IPCResponseExceptionInfo, ByVal innerIPCException As RAOutputRemoteException)
    MyBase.New(String.Format("{0}: {1}", ipcExceptionInfo.TheClassName, ipcExceptionInfo.TheMessage), innerIPCException)
    Me._ipcExceptionInfo = ipcExceptionInfo
  End Sub

  ''' <summary>
  ''' Returns the recorded remote stack trace, not the place where this object was thrown.
  ''' </summary>
  Public Overrides ReadOnly Property StackTrace() As String
    Get
      Return TheIPCExceptionInfo.TheStackTrace
    End Get
  End Property

  Public Overrides ReadOnly Property Message() As String
    Get
      Return String.Format("{0}: {1}", TheIPCExceptionInfo.TheClassName, TheIPCExceptionInfo.TheMessage)
    End Get
  End Property

  ''' <summary>
  ''' Source is prefixed with 'output.exe: ' and assignments are ignored, so the remote source
  ''' always shows.
  ''' </summary>
  Public Overrides Property Source() As String
    Get
      Return String.Format("output.exe: {0}", TheIPCExceptionInfo.TheSource)
    End Get
    Set(value As String)
      'ignore changes
    End Set
  End Property
End Class
