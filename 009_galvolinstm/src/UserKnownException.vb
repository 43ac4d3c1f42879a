''' <summary>
''' Exception type for this assembly's own use, offering the three standard Exception constructors.
''' </summary>
Friend Class UserKnownException
  Inherits Exception

  Public Sub New()
  End Sub
  Public Sub New(message As String)
    MyBase.New(message)
  End Sub
  Public Sub New(message As String, innerException As Exception)
    MyBase.New(message, innerException)
  End Sub
End Class
