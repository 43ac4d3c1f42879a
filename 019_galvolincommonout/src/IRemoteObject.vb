' Declares a disposable remote object that reports whether it is alive.
Imports System.ServiceModel

Public Interface IRemoteObject
    Inherits IDisposable

    ReadOnly Property IsAlive() As Boolean
End Interface
