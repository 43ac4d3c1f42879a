Friend Class Retry
    ''' <summary>
    ''' Calls the specified Action <paramref name="action"/> until it can be completed absent any unhandled exceptions.
    ''' If the specified Action can't be completed <paramref name="numMaxRetries"/> times then
    '''   throws an AggregateException containing the exceptions from the attempts.
    ''' </summary>
    Public Shared Function [Do](action As Action, Optional numMaxRetries As Integer = 10, Optional waitMsBetweenTries As Integer = 100) As List(Of Exception)
        Dim exes As List(Of Exception) = Nothing
        For i As Integer = 0 To numMaxRetries - 1
            Try
                action.Invoke()
                Return exes
            Catch ex As Exception
                If exes Is Nothing Then exes = New List(Of Exception)
                exes.Add(ex)
                If i < numMaxRetries - 1 Then
                    ' There is no wait after the last attempt, so the default ten attempts wait 9
                    ' × 100 ms = 900 ms in total.
                    Threading.Thread.Sleep(waitMsBetweenTries)
                End If
            End Try
        Next i
        Throw New AggregateException(exes)
    End Function

End Class
