' Runs a delegate and calls it again whenever it throws an IOException, sleeping between attempts.
' With the defaults of 10 and 100, that is at most 10 calls and 9 pauses, about 900 ms. When the
' last attempt also fails, a TimeoutException wrapping the IOException is thrown, while any other
' exception propagates at once.
Imports System.IO
Imports System.Threading

Friend Class RetryOnIOExceptionExecutor
    Private ReadOnly _attempts As Integer
    Private ReadOnly _sleepMsBetweenAttemps As Integer

    Public Sub New(Optional ByVal attempts As Integer = 10, Optional ByVal sleepMsBetweenAttemps As Integer = 100)
        _attempts = attempts
        _sleepMsBetweenAttemps = sleepMsBetweenAttemps
    End Sub

    Public Sub Execute(func As System.Action)
        Me.Execute(Function()
                       func.Invoke()
                       Return 0
                   End Function)
    End Sub

    Public Function Execute(Of T)(func As Func(Of T)) As T
        ' The counter is local, so nested Execute calls on the same instance each get their own
        ' full set of attempts.
        Dim retryCount As Integer = 0

        Do
            Try
                Return func.Invoke()
            Catch ex As Exception
                If TypeOf ex Is IOException Then
                    retryCount += 1
                    If retryCount < _attempts Then
                        Thread.Sleep(_sleepMsBetweenAttemps)
                        Continue Do
                    End If
                    Throw New TimeoutException("retry timeout because of IOException: " & ex.Message, ex)
                End If
                Throw
            End Try
        Loop While retryCount < _attempts

        Throw New Exception
    End Function

End Class
