Namespace common.ramain.Model
''' <summary>Common part of the RMO settings: a name and whether it still has to be read from the server.</summary>
Public MustInherit Class RmoServiceBase
    Public Property Name As String
    Public Property IsNew As Boolean
End Class

''' <summary>An RMO service: a switch (Active/Locked) or, with IsCountService, a counter.</summary>
Public Class RmoService
    Inherits RmoServiceBase

    Public Sub New(name As String, Optional isCountService As Boolean = False)
        Me.Name = name
        Me.IsCountService = isCountService
        Me.IsNew = True
    End Sub

    Public ReadOnly Property IsCountService As Boolean
    Public Property Active As Boolean
    Public Property Locked As Boolean
    Public Property Count As Integer
End Class

''' <summary>A mobile device registered for a user.</summary>
Public Class RmoMobileDevice
    Public Property Id As String
    Public Property Name As String
    Public Property Type As String
    Public Property RegistrationDate As Date
    Public Property IsEnabledByAdmin As Boolean
End Class

''' <summary>The mobile devices registered for a user.</summary>
Public Class RmoServiceRegisteredDevices
    Inherits RmoServiceBase

    Public Sub New()
        Me.Name = "RmoDevices"
        Me.IsNew = True
    End Sub

    Public Property Devices As List(Of RmoMobileDevice) = New List(Of RmoMobileDevice)()
End Class

''' <summary>Whether the user has an e-mail address for de-synchronisation.</summary>
Public Class RmoServiceDeSyncEmailAddress
    Inherits RmoServiceBase

    Public Sub New()
        Me.Name = "DeSyncEmailAddress"
        Me.IsNew = True
    End Sub

    Public Property Exists As Boolean
End Class

''' <summary>
''' A user's RMO settings: the services GoAp (mobile access) and GoApp (RA-Box), the registered
''' devices and the de-sync e-mail state. Controller.RmoServiceSettings in 024 loads and saves them.
''' </summary>
Public Class RmoServiceSettings
    Public Sub New(user As IRABenutzer)
        Me.User = user
        Me.Reset()
    End Sub

    Public Property User As IRABenutzer
    Public Property LastRefresh As Date
    Public Property IsChanged As Boolean
    Public Property GoAp As RmoService
    Public Property GoApp As RmoService
    Public Property RegisteredDevices As RmoServiceRegisteredDevices
    Public Property DeSyncEmailAddress As RmoServiceDeSyncEmailAddress

    Public ReadOnly Property Services As IEnumerable(Of RmoService)
        Get
            Return {GoAp, GoApp}
        End Get
    End Property

    ''' <summary>Drops all loaded values, so the settings are read again.</summary>
    Public Sub Reset()
        GoAp = New RmoService("GoAp")
        GoApp = New RmoService("GoApp")
        RegisteredDevices = New RmoServiceRegisteredDevices()
        DeSyncEmailAddress = New RmoServiceDeSyncEmailAddress()
        LastRefresh = Date.MinValue
        IsChanged = False
    End Sub
End Class
End Namespace
