' Logical AND node of a full-text query tree, combining two IQueryCommand operands both to match a
' string and to render query text.
Namespace Data.Fulltext.QueryCommands

    Public Class AndQueryCommand : Implements IBinaryQueryCommand
        Public Sub New()

        End Sub

        Public Sub New(firstOperand As IQueryCommand, secondOperand As IQueryCommand)
            Me.FirstOperand = firstOperand
            Me.SecondOperand = secondOperand
        End Sub

        Public Property FirstOperand As IQueryCommand Implements IBinaryQueryCommand.FirstOperand

        Public Property SecondOperand As IQueryCommand Implements IBinaryQueryCommand.SecondOperand

        Public Function Compare(expression As String) As Boolean Implements IQueryCommand.Compare
            Dim result As Boolean = False

            ' Both operands must be set, otherwise the result is False. The non-short-circuit And
            ' calls both Compare methods even when the first already returned False.
            If Me.FirstOperand IsNot Nothing AndAlso Me.SecondOperand IsNot Nothing Then
                result = Me.FirstOperand.Compare(expression) And Me.SecondOperand.Compare(expression)
            End If

            Return result
        End Function

        Public Function Format(var As String, expression As String) As String Implements IQueryCommand.Format
            Dim result As String

            ' A missing operand yields an empty string. With operands that format to a and b, the
            ' result is "(a AND b)".
            If Me.FirstOperand IsNot Nothing AndAlso Me.SecondOperand IsNot Nothing Then
                result = String.Format("({0} AND {1})", Me.FirstOperand.Format([var], expression), Me.SecondOperand.Format([var], expression))
            Else
                result = String.Empty
            End If

            Return result
        End Function
    End Class
End Namespace
