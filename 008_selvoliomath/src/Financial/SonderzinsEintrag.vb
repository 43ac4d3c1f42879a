' Pairs a first day with a rate; Zinsrechner adds that rate to its base rate from ErsterTag until
' the day before the next entry's ErsterTag.
Namespace Financial

Public Class SonderzinsEintrag
    Private _ErsterTag As DateTime
    Private _Zinssatz As Double


    ''' <summary>
    ''' The parameterless constructor leaves ErsterTag at DateTime.MinValue and Zinssatz at 0.0.
    ''' </summary>
    Public Sub New()
    End Sub

    Public Sub New(ByVal dtErsterTag As DateTime, ByVal dZinssatz As Double)
        Me.ErsterTag = dtErsterTag
        Me.Zinssatz = dZinssatz
    End Sub

    Public Property ErsterTag() As DateTime
        Get
            Return _ErsterTag
        End Get
        Set(value As DateTime)
            _ErsterTag = value
        End Set
    End Property


    Public Property Zinssatz() As Double
        Get
            Return _Zinssatz
        End Get
        Set(value As Double)
            _Zinssatz = value
        End Set
    End Property

    Public Overrides Function ToString() As String
        ' Prints the date in short date format and the rate in fixed-point format.
        Return String.Format("SonderzinsEintrag({0:d},{1:F})", _ErsterTag, _Zinssatz)
    End Function
End Class

End Namespace
