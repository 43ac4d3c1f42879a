''' <summary>
''' One counter shared process-wide by every user of the class, starting at 0.
''' </summary>
Public Class SchriftfeldGlobalsClass
    Public Shared cSchriftfeldOpen As Integer = 0

End Class
