' The x08 Document groups three replaceable parts: an Object data document and this namespace's
' Participants and GovData. Each is created with the instance, so none reads as Nothing until a
' caller assigns Nothing.
Namespace elitxml.x08
Public Class Document

    Private _disposed As Boolean = False

#Region "Privater Status"

#End Region

#Region "Eigenschaften und Variablen"
    Private _elitDataDocument As Object = New Object
    Public Property elitDataDocument() As Object
        Get
            Return Me._elitDataDocument
        End Get
        Set(value As Object)
            Me._elitDataDocument = value
        End Set
    End Property

    ''' <summary>
    ''' Participants and GovData resolve to the empty classes declared in this x08 namespace, not
    ''' the x06 or x13 ones.
    ''' </summary>
    Private _elitXMLParticipants As Participants = New Participants
    Public Property ElitXMLParticipants() As Participants
        Get
            Return Me._elitXMLParticipants
        End Get
        Set(ByVal Value As Participants)
            Me._elitXMLParticipants = Value
        End Set
    End Property

    Private _elitXMLGovData As GovData = New GovData
    Public Property ElitXMLGovData() As GovData
        Get
                Return Me._elitXMLGovData
        End Get
        Set(ByVal Value As GovData)
            Me._elitXMLGovData = Value
        End Set
    End Property


#End Region

End Class

Namespace Components
End Namespace

Public Class GovData


End Class


Public Class Participants

End Class
End Namespace
