Imports System.IO
Imports System.Threading

Namespace common
    ''' <summary>
    ''' Opens the suite's data files (indexes, job and document files). A file that another process
    ''' holds open is tried again for a while before the open fails; the error then names the file
    ''' and what was to be done with it.
    ''' </summary>
    Public Module Streams
        Private Const RetryCount As Integer = 20
        Private Const RetryDelayMs As Integer = 100

        ''' <summary>Read opens an existing file, Write creates or replaces it, ReadWrite opens or creates it.</summary>
        Public Function CreateFileStream(path As String, bufferSize As Integer, access As FileAccess, share As FileShare, options As FileOptions, displayName As String, action As String) As FileStream
            Dim mode As FileMode = If(access = FileAccess.Read, FileMode.Open, If(access = FileAccess.Write, FileMode.Create, FileMode.OpenOrCreate))
            Return Open(path, mode, access, share, bufferSize, options, displayName, action)
        End Function

        Public Function CreateFileStream(path As String, bufferSize As Integer, mode As FileMode, access As FileAccess, share As FileShare, options As FileOptions) As FileStream
            Return Open(path, mode, access, share, bufferSize, options, path, Nothing)
        End Function

        Public Function CreateReadOnlyFileStream(path As String, bufferSize As Integer, share As FileShare, options As FileOptions, displayName As String, action As String) As FileStream
            Return Open(path, FileMode.Open, FileAccess.Read, share, bufferSize, options, displayName, action)
        End Function

        Private Function Open(path As String, mode As FileMode, access As FileAccess, share As FileShare, bufferSize As Integer, options As FileOptions, displayName As String, action As String) As FileStream
            Dim attempt As Integer = 0
            Do
                Try
                    Return New FileStream(path, mode, access, share, bufferSize, options)
                Catch ex As IOException When Not (TypeOf ex Is FileNotFoundException OrElse TypeOf ex Is DirectoryNotFoundException)
                    ' Locked by another process: wait and try again, then report.
                    attempt += 1
                    If attempt >= RetryCount Then
                        Throw New IOException(If(String.IsNullOrEmpty(action), "", action & ": ") & "Die Datei """ & displayName & """ ist in Benutzung.", ex)
                    End If
                    Thread.Sleep(RetryDelayMs)
                End Try
            Loop
        End Function
    End Module
End Namespace
