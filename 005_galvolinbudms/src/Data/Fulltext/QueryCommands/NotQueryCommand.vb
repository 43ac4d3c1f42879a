' Logical NOT node of a full-text query tree, inverting its single operand's match and wrapping
' its query text as "(NOT x)".
Namespace Data.Fulltext.QueryCommands
    Public Class NotQueryCommand : Implements IQueryCommand
        Public Sub New()

        End Sub

        Public Sub New(operand As IQueryCommand)
            Me.Operand = operand
        End Sub

        Public Property Operand As IQueryCommand

        Public Function Compare(expression As String) As Boolean Implements IQueryCommand.Compare
            If Me.Operand IsNot Nothing Then
                Return Not Me.Operand.Compare(expression)
            End If
            ' With no operand the node matches nothing rather than everything, and Format below
            ' returns an empty string.
            Return False
        End Function

        Public Function Format(var As String, expression As String) As String Implements IQueryCommand.Format
            If Me.Operand IsNot Nothing Then
                Return String.Format("(NOT {0})", Me.Operand.Format([var], expression))
            End If
            Return String.Empty
        End Function
    End Class
End Namespace
