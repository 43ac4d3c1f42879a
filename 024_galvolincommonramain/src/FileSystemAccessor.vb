Imports System.IO

''' <summary>
''' Runs a file access again while the file is held by another process (IOException), up to the
''' given number of attempts, 50 ms apart; the last failure reaches the caller.
''' </summary>
Friend NotInheritable Class FileSystemAccessor

    Private Const WaitMs As Integer = 50

    Public Shared Sub TryAccess(access As Action, attempts As Integer)
        For attempt As Integer = 1 To attempts
            Try
                access()
                Return
            Catch ex As IOException When attempt < attempts
                Threading.Thread.Sleep(WaitMs)
            End Try
        Next
    End Sub

    Public Shared Sub TryAccess(access As Action(Of Object), argument As Object, attempts As Integer)
        TryAccess(Sub() access(argument), attempts)
    End Sub

    Public Shared Function TryAccess(access As Func(Of Object, Object), argument As Object, attempts As Integer) As Object
        Dim result As Object = Nothing
        TryAccess(Sub() result = access(argument), attempts)
        Return result
    End Function

    Public Shared Sub TryAccess(access As Action(Of MemoryStream, String), fileName As String, content As MemoryStream, attempts As Integer)
        TryAccess(Sub() access(content, fileName), attempts)
    End Sub
End Class
