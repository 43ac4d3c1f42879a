' Logical OR node of a full-text query tree. Unlike the AND node, either operand may be missing,
' and the one that is present still decides the result.
Imports System.Text

Namespace Data.Fulltext.QueryCommands
    Public Class OrQueryCommand : Implements IBinaryQueryCommand
        Public Sub New()

        End Sub

        Public Sub New(firstOperand As IQueryCommand)
            Me.FirstOperand = firstOperand
        End Sub

        Public Sub New(firstOperand As IQueryCommand, secondOperand As IQueryCommand)
            Me.FirstOperand = firstOperand
            Me.SecondOperand = secondOperand
        End Sub

        Public Property FirstOperand As IQueryCommand Implements IBinaryQueryCommand.FirstOperand

        Public Property SecondOperand As IQueryCommand Implements IBinaryQueryCommand.SecondOperand

        Public Function Compare(expression As String) As Boolean Implements IQueryCommand.Compare
            ' Starting at False means no operands gives no match. Or, unlike OrElse, runs the
            ' second Compare even after a True.
            Dim result As Boolean = False

            If Me.FirstOperand IsNot Nothing Then
                result = Me.FirstOperand.Compare(expression)
            End If

            If Me.SecondOperand IsNot Nothing Then
                result = result Or Me.SecondOperand.Compare(expression)
            End If

            Return result
        End Function

        Public Function Format(var As String, expression As String) As String Implements IQueryCommand.Format
            Dim result As New StringBuilder(50)

            If Me.FirstOperand IsNot Nothing Then
                result.Append(Me.FirstOperand.Format([var], expression))
            End If

            If Me.SecondOperand IsNot Nothing Then
                ' The separator is added only after non-empty text, so an empty first operand
                ' leaves no leading " OR ".
                If (result.Length > 0) Then
                    result.Append(" OR ")
                End If

                result.Append(Me.SecondOperand.Format([var], expression))
            End If

            ' Parentheses wrap only non-empty output: operands "a" and "b" give "(a OR b)", only
            ' "b" gives "(b)", and none gives an empty string.
            If (result.Length > 0) Then
                result.Insert(0, "(")
                result.Append(")")
            End If

            Return result.ToString()
        End Function
    End Class
End Namespace
