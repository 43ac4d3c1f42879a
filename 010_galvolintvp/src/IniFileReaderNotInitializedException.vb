''' <summary>
''' Exception for an IniFileReader used before initialisation; Message always returns one fixed
''' text, however it was constructed.
''' </summary>
Friend Class IniFileReaderNotInitializedException : Inherits ApplicationException
    Public Sub New()

    End Sub

    Public Overrides ReadOnly Property Message() As String
        Get
            Return "The IniFileReader instance has not been properly initialized."
        End Get
    End Property
End Class
