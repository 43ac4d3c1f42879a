' Carries one protocol entry to event listeners: free-text action, source, destination, info text
' and state, plus a list of components with their weights. The list reference is read-only, so
' every listener works on the same list instance.
Namespace Data.Protocol
    Friend Class ProtocolEventArgs
        Inherits EventArgs
        Public Sub New()

        End Sub

    ''' <summary>
    ''' Each string property is a plain wrapper around its field with no checks, so any value,
    ''' Nothing included, is accepted.
    ''' </summary>
    Public Property Action() As String
      Get
        Return _Action
      End Get
      Set(ByVal Value As String)
        _Action = Value
      End Set
    End Property
    Private _Action As String

    Public Property Source() As String
      Get
        Return _Source
      End Get
      Set(ByVal Value As String)
        _Source = Value
      End Set
    End Property
    Private _Source As String

    Public Property Destination() As String
      Get
        Return _Destination
      End Get
      Set(ByVal Value As String)
        _Destination = Value
      End Set
    End Property
    Private _Destination As String

    Public Property InfoText() As String
      Get
        Return _InfoText
      End Get
      Set(ByVal Value As String)
        _InfoText = Value
      End Set
    End Property
    Private _InfoText As String

    Public Property State() As String
      Get
        Return _State
      End Get
      Set(ByVal Value As String)
        _State = Value
      End Set
    End Property
    Private _State As String

    ''' <summary>The parts of the entry, each with its weight; a listener may lower it (e.g. to Warning).</summary>
    Public ReadOnly Property Components As New List(Of Component)

    ''' <summary>
    ''' Type stays Info, the first enum member, until it is set; Text is free text.
    ''' </summary>
    Public Class Component
      Public Enum ComponentType
        Info
        Warning
        [Error]
      End Enum

      Public Property Type As ComponentType
      Public Property Text As String
    End Class
  End Class
End Namespace
