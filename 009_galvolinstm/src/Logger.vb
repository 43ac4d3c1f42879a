' Appends timestamped lines to a temporary log file in the LOGFILES folder of the data path read
' from the current user's registry, retrying with 100 ms pauses while the file cannot be opened.
' Messages pass through a shared queue, so lines that could not be written stay queued and are
' flushed in order by the next successful Append. Clear deletes a log created on an earlier day
' unless the flag file exists. All members are Shared, and the paths are fixed when the type is
' first used.
Imports System.IO

Friend Class Logger
    Private Shared logPath As String = System.IO.Path.Combine(get_dat_path(), "LOGFILES")
    Private Shared logFilePath As String = logPath & "\~STM.LOG.TMP"
    Private Shared flgFilePath As String = logPath & "\STM.FLG"
    Private Shared messageQueue As Queue(Of String)

    Private Shared Function get_dat_path() As String
        Dim registryKey As Microsoft.Win32.RegistryKey
        registryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\\SELVOLIO\\SELVOLIO\\Global")
        ' The DATPATH value is lowercased. If the value is absent the path is empty, and the log
        ' folder becomes the relative "LOGFILES".
        Return registryKey.GetValue("DATPATH", "").ToString.ToLower
    End Function

    Friend Shared Sub Clear()
        For i As Integer = 0 To 10
            Try
                If IO.File.Exists(flgFilePath) = False Then
                    If IO.File.Exists(logFilePath) = True Then
                        ' Comparing creation days as dd.MM.yyyy text ignores the time of day. A
                        ' log created yesterday at 23:59 is deleted today; one created this
                        ' morning is kept.
                        If IO.File.GetCreationTime(logFilePath).ToString("dd.MM.yyyy") <> Date.Now.ToString("dd.MM.yyyy") Then
                            IO.File.Delete(logFilePath)
                        End If
                    End If
                End If
            Catch ex As Exception
                Threading.Thread.Sleep(100)
            End Try
        Next
    End Sub
    ''' <summary>
    ''' With important set, the queued write gets 21 attempts (0 To 20) instead of 6 (0 To 5). If
    ''' all of them fail, this one line is written directly, with up to 11 further attempts.
    ''' </summary>
    Friend Shared Sub Append(logText As String, important As Boolean)
        Dim appended As Boolean = False
        If messageQueue Is Nothing Then
            Try
                messageQueue = New Queue(Of String)
            Catch ex As Exception

            End Try

        End If
        If Not messageQueue Is Nothing Then
            messageQueue.Enqueue(Date.Now.ToString("dd.MM.yyyy HH:mm:ss") & " - " & logText)
            Dim try_count As Integer = 5
            If important Then try_count = 20
            For i As Integer = 0 To try_count
                Try
                    Dim writer As StreamWriter = IO.File.AppendText(logFilePath)
                    Try
                        ' Draining the whole queue writes lines left over from earlier failed
                        ' calls before this one, keeping their order. Appended is set even if
                        ' writing stops partway; the remaining lines stay queued.
                        While messageQueue.Count > 0
                            writer.WriteLine(messageQueue.Dequeue())
                        End While

                    Catch ex As Exception

                    End Try
                    writer.Close()
                    writer.Dispose()
                    appended = True
                Catch ex As Exception
                    Threading.Thread.Sleep(100)
                    Continue For
                End Try
                Exit For
            Next
        End If
        If appended = False Then
            If important Then
                For i As Integer = 0 To 10
                    Try
                        Dim writer As StreamWriter = File.AppendText(logFilePath)
                        writer.WriteLine(Date.Now.ToString("dd.MM.yyyy HH:mm:ss") & " - " & logText)
                        writer.Close()
                        writer.Dispose()
                    Catch ex As Exception
                        Threading.Thread.Sleep(100)
                        Continue For
                    End Try
                    Exit For
                Next
            End If

        End If
    End Sub
    Public Shared Sub AppendEx(Text As String, ex As Exception)

    End Sub
    Public Shared Sub AppendEx1(Text As String, ex As Exception)
        ' Sent as important, so it gets the longer retry and the direct fallback write. The entry
        ' holds the caller's text, the message and the full exception text, separated by blank
        ' lines.
        Logger.Append(vbNewLine & Text & " error: " & ex.Message & vbNewLine & vbNewLine & "details:" & vbNewLine & ex.ToString() & vbNewLine, True)
    End Sub

End Class
