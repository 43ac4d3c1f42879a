Imports System.IO
Imports System.Net
Imports System.Text
Imports System.Text.RegularExpressions

Namespace IFilter

    ''' <summary>
    ''' The text of a file for the full-text index: plain text files as they are, HTML and XML
    ''' without their markup, RTF without its control words, PDF through the PDF library.
    ''' </summary>
    Public Class DefaultParser
        Private Shared ReadOnly PlainText As String() = {".txt", ".csv", ".log", ".ini"}
        Private Shared ReadOnly Markup As String() = {".htm", ".html", ".xml"}

        Public Shared Function IsParseable(filename As String) As Boolean
            Dim ext = Path.GetExtension(filename).ToLowerInvariant()
            Return PlainText.Contains(ext) OrElse Markup.Contains(ext) OrElse ext = ".rtf" OrElse ext = ".pdf"
        End Function

        Public Shared Function Extract(filename As String) As String
            Dim ext = Path.GetExtension(filename).ToLowerInvariant()
            If ext = ".pdf" Then
                Using conversion As New FileConversion()
                    Return conversion.ExtractTextFromPDF(filename)
                End Using
            End If
            ' Without a byte order mark the file is read as Windows-1252, as are RTF's \'xx escapes.
            Dim ansi = Encoding.GetEncoding(1252)
            Dim text = File.ReadAllText(filename, ansi)
            If Markup.Contains(ext) Then
                text = Regex.Replace(text, "<(script|style)[^>]*>.*?</\1>", " ", RegexOptions.Singleline Or RegexOptions.IgnoreCase)
                text = WebUtility.HtmlDecode(Regex.Replace(text, "<[^>]*>", " "))
            ElseIf ext = ".rtf" Then
                text = Regex.Replace(text, "\{\\(fonttbl|colortbl|stylesheet|info)([^{}]|\{[^{}]*\})*\}", "")
                text = Regex.Replace(text, "\\'([0-9a-fA-F]{2})", Function(m) ansi.GetString({Convert.ToByte(m.Groups(1).Value, 16)}))
                text = Regex.Replace(text, "\\(par|line)\b ?", vbCrLf)
                text = Regex.Replace(text, "\{\\\*[^{}]*\}|\\[a-zA-Z]+-?\d* ?|[{}]", "")
            End If
            Return Regex.Replace(text, "[ \t]+", " ").Trim()
        End Function
    End Class
End Namespace
