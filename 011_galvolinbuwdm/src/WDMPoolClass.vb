''' <summary>
''' Holds one pool's data as plain backing fields behind read/write properties. PoolId, Referat and
''' Beschreibung also serve the IWDMPool interface, while PoolGUID and EuroClean are reachable only
''' through this class type. Every setter stores its value as given except PoolGUID's.
''' </summary>
Public Class WDMPoolClass
    Implements IWDMPool

    Private mlPoolID As Integer
    Private msPoolGUID As String
    Private mlReferat As Integer
    Private msBeschreibung As String
    Private mbEuroClean As Boolean

    Public Property PoolId As Integer Implements IWDMPool.PoolId
        Get
            PoolId = mlPoolID
        End Get
        Set
            mlPoolID = Value
        End Set
    End Property

    Public Property PoolGUID As String
        Get
            PoolGUID = msPoolGUID
        End Get
        Set
            ' Upper-casing on write means the stored GUID text is in one case no matter how it was
            ' supplied.
            msPoolGUID = UCase$(Value)
        End Set
    End Property

    Public Property Referat As Integer Implements IWDMPool.Referat
        Get
            Referat = mlReferat
        End Get
        Set
            mlReferat = Value
        End Set
    End Property

    Public Property Beschreibung As String Implements IWDMPool.Beschreibung
        Get
            Beschreibung = msBeschreibung
        End Get
        Set
            msBeschreibung = Value
        End Set
    End Property

    Public Property EuroClean As Boolean
        Get
            EuroClean = mbEuroClean
        End Get
        Set
            mbEuroClean = Value
        End Set
    End Property

End Class
