''' <summary>
''' Two small value holders: one keeps an account range as integer From and To bounds, and the other
''' keeps a single account number as text.
''' </summary>
Friend Class SaldenNichtfortschreiben
    Private m_Kontovon As Integer
    Private m_KontoBis As Integer

    Public Property KontoVon() As Integer
        Get
            Return m_Kontovon
        End Get
        Set(Value As Integer)
            m_Kontovon = Value
        End Set
    End Property

    Public Property KontoBis() As Integer
        Get
            Return m_KontoBis
        End Get
        Set(Value As Integer)
            m_KontoBis = Value
        End Set
    End Property

  ''' <summary>
  ''' Both bounds are stored unchanged; a reversed pair such as 5000, 4000 is kept as given.
  ''' </summary>
  Sub New(iKontoVon As Integer, iKontoBis As Integer)
        m_Kontovon = iKontoVon
        m_KontoBis = iKontoBis
    End Sub


End Class

Public Class KontoAenderung
    Private m_sKontonummer As String

    Public Property sKontonummer() As String
        Get
            Return m_sKontonummer
        End Get
        Set(Value As String)
            m_sKontonummer = Value
        End Set
    End Property

    Sub New(sKontonummer As String)
        m_sKontonummer = sKontonummer
    End Sub

End Class
