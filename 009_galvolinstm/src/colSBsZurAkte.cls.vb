''' <summary>
''' Serializable list of clsSBsZurAkte entries, each pairing an sAktensachbearbeiter string with an
''' integer lReihenfolge. Nothing here sorts by lReihenfolge, so list order is the order in which
''' callers add entries.
''' </summary>
<Serializable()> Public Class colSBsZurAkte
    Inherits List(Of clsSBsZurAkte)

    Public Sub New()
    End Sub
End Class

<Serializable()> Public Class clsSBsZurAkte

    Public Sub New()
    End Sub

    Private m_sAktensachbearbeiter As String
    Public Property sAktensachbearbeiter() As String
        Get
            sAktensachbearbeiter = m_sAktensachbearbeiter
        End Get
        Set(ByVal value As String)
            m_sAktensachbearbeiter = value
        End Set
    End Property

    Private m_lReihenfolge As Integer
    Public Property lReihenfolge() As Integer
        Get
            lReihenfolge = m_lReihenfolge
        End Get
        Set(ByVal value As Integer)
            m_lReihenfolge = value
        End Set
    End Property

End Class
