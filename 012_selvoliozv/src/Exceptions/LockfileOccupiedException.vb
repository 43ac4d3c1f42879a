Namespace Exceptions
	''' <summary>
	''' Exception if a lockfile is occupied.
	''' </summary>
    <Serializable()>
    Public Class LockfileOccupiedException
        Inherits Exception

		''' <summary>Lockfilename</summary>
		Public Property Lockfile As String

		''' <summary>User occupied the lockfile. -1 if no user is given.</summary>
		Public Property LockfileOwner As Integer

		''' <summary>
		''' Owner -1 means no user is known.
		''' </summary>
		Public Sub New(ByVal lockfile As String)
			MyBase.New(String.Format("Das Lockfile {0} wurde bereits okkupiert.", lockfile))
			LockfileOwner = -1
			Me.Lockfile = lockfile
		End Sub

		''' <summary>
		''' errorText is used unchanged as the exception message.
		''' </summary>
		Public Sub New(ByVal lockfile As String, ByVal lockfileOwner As Integer, ByVal errorText As String)
			MyBase.New(errorText)
			Me.LockfileOwner = lockfileOwner
			Me.Lockfile = lockfile
		End Sub
	End Class
End Namespace
