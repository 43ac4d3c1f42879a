' Leaf query node that matches a string equal to its Text and renders an exact-match term.
Imports System
Imports System.Text

Namespace Data.Fulltext.QueryCommands

    Public Class SimpleTextEqualQueryCommand : Implements ISimpleTextQueryCommand
        Public Sub New()

        End Sub

        Public Sub New(text As String)
            Me.Text = text
        End Sub

        Public Property Text As String Implements ISimpleTextQueryCommand.Text

        Public Function Compare(expression As String) As Boolean Implements IQueryCommand.Compare
            ' The comparison ignores case, and two Nothing values count as equal.
            Return String.Compare(expression, Me.Text, True).Equals(0)
        End Function

        Public Function Format(var As String, expression As String) As String Implements IQueryCommand.Format
            Dim result As New StringBuilder(50)

            ' Format uses the expression argument, not Text. An empty expression gives "".
            ' Otherwise var "title" and expression "abc" give title="abc", and an empty var leaves
            ' just "abc" in quotes.
            If Not String.IsNullOrEmpty(expression) Then
                If Not String.IsNullOrEmpty([var]) Then
                    result.Append([var])
                    result.Append("=")
                End If

                result.Append("""")
                result.Append(expression)
                result.Append("""")
            End If

            Return result.ToString()
        End Function
    End Class
End Namespace
