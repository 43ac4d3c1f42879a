' Holds plain statistics values for a balance list: counts of accounts, bookings and maximum
' bookings as integers, and open total receivables and RA costs as Double. Each property only
' reads and writes its backing field, with no validation or computation.
Namespace Salden
Public Class Saldenlistenstatistik

    ''' <summary>
    ''' Backing fields stay zero until their properties are set.
    ''' </summary>
    Private _Konten As Integer
    Private _OffeneGesamtforderungen As Double

    Private _Buchungen As Integer
    Private _MaximaleBuchungen As Integer
    Private _RAKosten As Double

    Public Property Konten() As Integer
        Get
            Return _Konten
        End Get
        Set(ByVal value As Integer)
            _Konten = value
        End Set
    End Property
    Public Property OffeneGesamtforderungen() As Double
        Get
            Return _OffeneGesamtforderungen
        End Get
        Set(ByVal value As Double)
            _OffeneGesamtforderungen = value
        End Set
    End Property

    Public Property Buchungen() As Integer
        Get
            Return _Buchungen
        End Get
        Set(ByVal value As Integer)
            _Buchungen = value
        End Set
    End Property

    Public Property MaximaleBuchungen() As Integer
        Get
            Return _MaximaleBuchungen
        End Get

        Set(ByVal value As Integer)
            _MaximaleBuchungen = value
        End Set
    End Property

    Public Property RAKosten() As Double
        Get
            Return _RAKosten
        End Get

        Set(ByVal value As Double)
            _RAKosten = value
        End Set
    End Property

End Class
End Namespace
