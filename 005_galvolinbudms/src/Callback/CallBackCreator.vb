Namespace Callback

    ''' <summary>
    ''' Carried by every ICallback and written with it when a job is serialized (XmlSerializer needs
    ''' the public parameterless constructor). Its callers set and read no members of it.
    ''' </summary>
    <Serializable()>
    Public Class CallBackCreator
    End Class

End Namespace
