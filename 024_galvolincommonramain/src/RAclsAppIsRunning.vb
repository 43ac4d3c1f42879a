''' <summary>
''' Finds a running program's top-level window by its caption (prefix) and class, and brings it to
''' the front when Activate is set; the search is RARuntime.RAAktiviereFenster's (Win32).
''' </summary>
Public Class RAclsAppIsRunning

    Public Property Activate As Boolean
    Public Property ClassName As String
    Public Property Caption As String
    ''' <summary>The window of the caller that asks.</summary>
    Public Property Handle_FirstWindow As Integer
    ''' <summary>The window found by vbApp_Is_Running, or 0.</summary>
    Public Property Handle_Window As Integer
    ''' <summary>Whether the found window is to be shown.</summary>
    Public Property Visible As Boolean

    Public Sub vbApp_Is_Running()
        Handle_Window = RARuntime.Instance.RAAktiviereFenster(Caption, ClassName, True, Not Activate)
    End Sub
End Class
