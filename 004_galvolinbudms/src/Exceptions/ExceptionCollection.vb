' RADMSException that also carries a sequence of exceptions and includes them in its ToString
' text. ToString starts from the base text and, when Exceptions holds items, appends each item's
' text with a marker on its first line so separate exceptions stand apart.
Imports System.Collections.Generic
Imports System.Text

Namespace Exceptions

Public Class ExceptionCollection
    Inherits common.contracts.Exceptions.RADMSException

    Public Sub New(message As String)
        MyBase.New(message)
    End Sub

    Public Sub New(message As String, inner As Exception)
        MyBase.New(message, inner)
    End Sub

    Public Property Exceptions As IEnumerable(Of Exception)

    Public Overrides Function ToString() As String
        Dim sb = New StringBuilder(MyBase.ToString())

        If Not Me.Exceptions.IsNullOrEmpty() Then
            sb.AppendLine()

            For Each ex As Exception In Me.Exceptions
                AppendInnerExeptions(sb, ex.ToString)
            Next
        End If

        Return sb.ToString()
    End Function

    Private Sub AppendInnerExeptions(ByVal sb As StringBuilder, ByVal text As String)
        If Not String.IsNullOrEmpty(text) Then
            Dim delimiters = New String() {vbCrLf}
            ' Splits only on vbCrLf, so "A" & vbCrLf & "B" becomes "> A" then "  B"; a lone line
            ' feed leaves the text in one piece.
            Dim lines = text.Split(delimiters, StringSplitOptions.None)
            Dim firstDelimiter = "> "
            For Each line As String In lines
                sb.AppendLine(firstDelimiter + line)
                firstDelimiter = "  "
            Next
        End If

    End Sub
End Class
End Namespace
