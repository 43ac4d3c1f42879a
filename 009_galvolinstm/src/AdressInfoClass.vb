' Holds an address number, a contact-person index and a pool path, and decides whether the address
' belongs to a data pool other than the workstation's own. Reset restores the empty state. The
' pool path falls back to the workstation pool path whenever it is empty.
Imports galvolin.common.ramain

Friend Class AdressInfoClass

    Public Sub New()
        Reset()
    End Sub

    Public Sub Reset()
        m_AdressNummer = 0
        m_PoolPath = String.Empty
        m_IndexAnsprechpartner = 0
    End Sub

    Private m_AdressNummer As Integer

    Public Property AdressNummer As Integer
        Get
            Return m_AdressNummer
        End Get
        Set(value As Integer)
            m_AdressNummer = value
        End Set
    End Property

    Private m_IndexAnsprechpartner As Integer

    Public Property IndexAnsprechpartner As Integer
        Get
            Return m_IndexAnsprechpartner
        End Get
        Set(value As Integer)
            m_IndexAnsprechpartner = value
        End Set
    End Property

    Private m_PoolPath As String

    Public Property Poolpath As String
        Get
            ' The runtime path is cached on first read. Later changes in the runtime are not seen
            ' until Reset or an assignment empties the field again.
            If String.IsNullOrEmpty(m_PoolPath) Then
                m_PoolPath = RARuntime.Instance.RAPlatz.sPoolPath
            End If
            Return m_PoolPath
        End Get
        Set(value As String)
            m_PoolPath = value
        End Set
    End Property

    ''' <summary>
    ''' Numbers from 89000 up to 199999 always give False. Any other number gives True only when
    ''' Poolpath differs, ignoring case, from the workstation path. After Reset, number 5000
    ''' therefore gives False.
    ''' </summary>
    Public Function IsDatenPoolAdresse() As Boolean
        If m_AdressNummer >= 89000 And m_AdressNummer < 200000 Then
            Return False
        End If

        Return String.Compare(Poolpath, RARuntime.Instance.RAPlatz.sPoolPath, True) <> 0
    End Function
End Class
