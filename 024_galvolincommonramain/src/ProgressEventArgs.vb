''' <summary>Progress in percent of loading the user list or the rights (LoadProgress events).</summary>
Public Class LoadProcessEventArgs
    Inherits EventArgs

    Public ReadOnly Property Progress As Integer

    Public Sub New(progress As Integer)
        Me.Progress = progress
    End Sub
End Class

''' <summary>Progress in percent of RACheck's scan of the lock files (CheckProgress event).</summary>
Public Class CheckProgressEventArgs
    Inherits EventArgs

    Public ReadOnly Property Progress As Integer

    Public Sub New(progress As Integer)
        Me.Progress = progress
    End Sub
End Class
