' Declares a factory that creates remote conversion objects for a given owner process id.
Imports System.ServiceModel

Public Interface IRemoteObjectFactory

    Function CreatRemoteFileConversionObject(ownerProcessId As Integer) As IRemoteFileConversion

End Interface
