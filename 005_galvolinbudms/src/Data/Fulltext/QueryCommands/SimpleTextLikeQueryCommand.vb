' Leaf query node that matches a string against its Text as a wildcard pattern and renders a like
' term.
Imports System
Imports System.Text

Namespace Data.Fulltext.QueryCommands

    Public Class SimpleTextLikeQueryCommand : Implements ISimpleTextQueryCommand
        Public Sub New()

        End Sub

        Public Sub New(text As String)
            Me.Text = text
        End Sub

        Public Property Text As String Implements ISimpleTextQueryCommand.Text

        Public Function Compare(expression As String) As Boolean Implements IQueryCommand.Compare
            ' Text is the pattern for VB's Like operator (*, ?, #, [ ]), and case sensitivity
            ' follows the file's Option Compare setting.
            Return expression Like Me.Text
        End Function

        Public Function Format(var As String, expression As String) As String Implements IQueryCommand.Format
            Dim result As New StringBuilder(50)

            If Not String.IsNullOrEmpty(expression) Then
                ' As in the equality node, var "title" and expression "ab*" give title like "ab*".
                If Not String.IsNullOrEmpty([var]) Then
                    result.Append([var])
                    result.Append(" like ")
                End If

                result.Append("""")
                result.Append(expression)
                result.Append("""")
            End If

            Return result.ToString()
        End Function
    End Class
End Namespace
