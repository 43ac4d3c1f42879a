''' <summary>A string of fixed length 1 (RARuntime.Fragment's separator): longer values are cut, shorter ones padded with a blank.</summary>
Friend Class StringLength1
    Private _value As String = " "

    Public Property Value As String
        Get
            Return _value
        End Get
        Set(value As String)
            _value = Left(If(value, String.Empty) & " ", 1)
        End Set
    End Property
End Class
