''' <summary>
''' Serializable list of clsInfo records, each holding an info type, a date and a running number.
''' The Friend constructor sets all three and an empty text, while the public constructor leaves
''' them at their type defaults. m_sInfoText has no property, so outside code can neither read nor
''' set it.
''' </summary>
<Serializable()> Public Class colInfoDatei
    Inherits List(Of clsInfo)


    Public Sub New()
    End Sub
End Class

<Serializable()> Public Class clsInfo

    Private m_lInfoTyp As Integer
    Public Property lInfoTyp() As Integer
        Get
            lInfoTyp = m_lInfoTyp
        End Get
        Set(ByVal value As Integer)
            m_lInfoTyp = value
        End Set
    End Property

    Private m_sInfoText As String


    Private m_dtInfoDatum As Date
    Public Property dtInfoDatum() As Date
        Get
            dtInfoDatum = m_dtInfoDatum
        End Get
        Set(ByVal value As Date)
            m_dtInfoDatum = value
        End Set
    End Property


    Private m_lLaufendeInfoNr As Integer
    Public Property lLaufendeInfoNr() As Integer
        Get
            lLaufendeInfoNr = m_lLaufendeInfoNr
        End Get
        Set(ByVal value As Integer)
            m_lLaufendeInfoNr = value
        End Set
    End Property

    Friend Sub New(ByVal Typ As Integer, ByVal Datum As Date, ByVal Infonr As Integer)
        Me.m_dtInfoDatum = Datum
        Me.m_lInfoTyp = Typ
        Me.m_lLaufendeInfoNr = Infonr
        Me.m_sInfoText = ""
    End Sub

    Public Sub New()
    End Sub

End Class
