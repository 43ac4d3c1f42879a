''' <summary>
''' Lets a class raise a startup event carrying TVP_StartupEventArgs.
''' </summary>
Public Interface TVEventSource
    Event StartupEvent(ByVal sender As Object, ByVal e As TVP_StartupEventArgs)
End Interface
