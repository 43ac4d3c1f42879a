' Appends one line per call to a fixed file and creates its directory first; File.AppendAllText
' without an encoding writes UTF-8 without a byte order mark.
Imports System.IO

Friend Class FileAppenderUtf8NoBom
    Implements IAppender

    Private _file As String

    Public Sub New(file As String)
        Me._file = file
    End Sub

    Public Sub Append(contents As String) Implements IAppender.Append
        Dim targetDirectory = Path.GetDirectoryName(_file)
        If Not Directory.Exists(targetDirectory) Then
            Directory.CreateDirectory(targetDirectory)
        End If
        File.AppendAllText(_file, contents & Environment.NewLine)
    End Sub

End Class
