' Declares two contracts: a factory that has a name and a file extension and builds callbacks from
' a file name or from free parameters, and the callback itself, which can be invoked, serialized
' to a file and cleaned up.
Namespace Callback

    Public Interface ICallBackFactory
        ReadOnly Property Name As String

        ReadOnly Property FileExtension As String

        Function CreateInstance(filename As String) As ICallback
        Function CreateInstance(ParamArray parameters As Object()) As ICallback
    End Interface

    Public Interface ICallback

        Property FileName As String

        Property CallBackCreator As CallBackCreator

        ReadOnly Property ID As String

        Property FileExtension As String

        Function Invoke() As Boolean

        Sub Serialize(file As String)

        Sub CleanUp()

    End Interface

End Namespace
