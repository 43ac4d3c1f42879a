' Read-only record of an attachment that holds a kind, a name and a timestamp, all fixed at
' construction.
Imports log4net

Namespace MessageCreator
Public Class Anlage

    Private _Art As AnlageArt
    Private _Datum As DateTime = DateTime.Now
    Private _Name As String

    Public Sub New(art As AnlageArt, name As String)
        _Art = art
        _Name = name
    End Sub

    ''' <summary>
    ''' Chains to the two-argument constructor first, so the explicit date then replaces the
    ''' DateTime.Now default set by the field initializer.
    ''' </summary>
    Public Sub New(art As AnlageArt, datum As DateTime, name As String)
        Me.New(art, name)
        _Datum = datum
    End Sub

    Public ReadOnly Property Art As AnlageArt
        Get
            Return _Art
        End Get
    End Property

    Public ReadOnly Property Datum As DateTime
        Get
            Return _Datum
        End Get
    End Property

    Public ReadOnly Property Name As String
        Get
            Return _Name
        End Get
    End Property

End Class
End Namespace
